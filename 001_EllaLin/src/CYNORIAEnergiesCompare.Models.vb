' Holds this form's private row types, which are plain property bags with no logic of their own.
' WEProperty, WEUnit, RMAsset and RMUnit each carry a PremiseID and a CompareValue string.
' DataChangedModel, RMNotInWEModel and WENotInRMModel repeat those fields under RM or WE prefixes,
' so one row can hold values from both sides at once.
Partial Public Class CYNORIAEnergiesCompare
    Inherits Form

    ''' <summary>
    ''' Combines every RMUnit field under RM prefixes with RMAssetID, WECompareValue and
    ''' UpdateStatus, so a single row can hold both sides' compare values.
    ''' </summary>
    Private Class DataChangedModel
        Public Property RMPropertyID As Integer
        Public Property RMPropertyShortName As String
        Public Property RMAssetID As Integer
        Public Property RMUnitID As Integer
        Public Property RMUnitName As String
        Public Property RMTenantID As Integer
        Public Property RMTenantName As String
        Public Property LastMoveInDate As Date
        ''' <summary>
        ''' Nullable, so a missing move-out date stays Nothing, whereas an unset LastMoveInDate
        ''' defaults to Date.MinValue.
        ''' </summary>
        Public Property LastMoveOutDate As Nullable(Of Date)
        Public Property RMPremiseID As String
        Public Property WECompareValue As String
        Public Property RMCompareUDFID As Integer
        Public Property RMCompareUDVID As Integer
        Public Property RMCompareValue As String
        Public Property UpdateStatus As String
    End Class

    ''' <summary>
    ''' Keeps only RM location and compare fields, with no tenant data and no WE value.
    ''' </summary>
    Private Class RMNotInWEModel
        Public Property RMPropertyID As Integer
        Public Property RMPropertyShortName As String
        Public Property RMAssetID As Integer
        Public Property RMUnitID As Integer
        Public Property RMUnitName As String
        Public Property RMPremiseID As String
        Public Property RMCompareUDFID As Integer
        Public Property RMCompareUDVID As Integer
        Public Property RMCompareValue As String
    End Class

    ''' <summary>
    ''' Every field is a String, because the WE-side types carry no integer IDs.
    ''' </summary>
    Private Class WENotInRMModel
        Public Property WEPropertyShortName As String
        Public Property WEUnitName As String
        Public Property WEPremiseID As String
        Public Property WECompareValue As String
    End Class

    Private Class WEProperty
        Public Property PropertyShortName As String
        Public Property MeterName As String
        Public Property PremiseID As String
        Public Property CompareValue As String
    End Class

    Private Class WEUnit
        Public Property PropertyShortName As String
        Public Property UnitName As String
        Public Property PremiseID As String
        Public Property CompareValue As String
    End Class

    ''' <summary>
    ''' Has no unit name, tenant or move dates, unlike RMUnit.
    ''' </summary>
    Private Class RMAsset
        Public Property PropertyID As Integer
        Public Property PropertyShortName As String
        Public Property AssetID As Integer
        Public Property PremiseID As String
        Public Property CompareUDFID As Integer
        Public Property CompareUDVID As Integer
        Public Property CompareValue As String
    End Class

    Private Class RMUnit
        Public Property PropertyID As Integer
        Public Property PropertyShortName As String
        Public Property UnitID As Integer
        Public Property UnitName As String
        Public Property TenantID As Integer
        Public Property TenantName As String
        Public Property LastMoveInDate As Date
        ''' <summary>
        ''' Stays Nothing when there is no move-out date, matching DataChangedModel.LastMoveOutDate.
        ''' </summary>
        Public Property LastMoveOutDate As Nullable(Of Date)
        Public Property PremiseID As String
        Public Property CompareUDFID As Integer
        Public Property CompareUDVID As Integer
        Public Property CompareValue As String
    End Class

End Class
