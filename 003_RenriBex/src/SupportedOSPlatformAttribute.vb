Namespace Global.System.Runtime.Versioning
    ''' <summary>
    ''' net48 has no SupportedOSPlatform attribute; this one lets the platform marks stand.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All, AllowMultiple:=True, Inherited:=False)>
    Friend NotInheritable Class SupportedOSPlatformAttribute
        Inherits Attribute
        Public Sub New(platformName As String)
            Me.PlatformName = platformName
        End Sub
        Public ReadOnly Property PlatformName As String
    End Class
End Namespace
