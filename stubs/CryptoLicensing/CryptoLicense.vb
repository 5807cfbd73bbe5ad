' Stand-in for the commercial LogicNP CryptoLicensing library, which can't be had here. It holds
' only the members the program calls, and it always refuses: no licence loads and no evaluation
' is granted, so the program's licence and evaluation checks stay in force.
Imports Microsoft.Win32

Namespace LogicNP.CryptoLicensing

    Public Enum LicenseStorageMode
        ToRegistry
    End Enum

    Public Class CryptoLicense
        Implements IDisposable

        Private ReadOnly _registryPath As String

        Public Property LicenseCode As String
        Public Property LicenseServiceURL As String

        Public Sub New(ByVal storageMode As LicenseStorageMode, ByVal registryPath As String)
            _registryPath = registryPath
        End Sub

        ''' <summary>Always False: this stand-in holds no licence.</summary>
        Public Function Load() As Boolean
            Return False
        End Function

        Public Function IsEvaluationLicense() As Boolean
            Return False
        End Function

        ''' <summary>Always False: no evaluation is granted.</summary>
        Public Function ShowEvaluationInfoDialog(ByVal dialog As EvaluationInfoDialog) As Boolean
            Return False
        End Function

        ''' <summary>Deletes the licence key stored under the current user's registry path.</summary>
        Public Sub Remove()
            Registry.CurrentUser.DeleteSubKeyTree(_registryPath, False)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class EvaluationInfoDialog
        Public Property ProductName As String
        Public Property PurchaseURL As String

        Public Sub New(ByVal license As CryptoLicense)
        End Sub
    End Class

End Namespace
