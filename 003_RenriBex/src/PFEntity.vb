''' <summary>
''' The entity types as numbers, as recurring charges and history notes carry them: a tenant is 1.
''' </summary>
Public Enum PFEntity
    piTenant = RentManagerAPIHelper.EntityType.EntityTypeTenant
End Enum
