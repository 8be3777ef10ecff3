Imports DevExpress.Skins
Imports System.ComponentModel

Public Class SkinRegistration

    Inherits Component
    Public Sub New()
        ' Makes the skins in the assembly defining RENVEVIA known to SkinManager.
        SkinManager.Default.RegisterAssembly(GetType(DevExpress.UserSkins.RENVEVIA).Assembly)
    End Sub

End Class
