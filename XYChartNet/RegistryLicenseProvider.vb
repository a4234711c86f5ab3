' Grants component licenses through the .NET LicenseProvider mechanism, choosing by usage mode. At
' design time, a license is issued only when a subkey named by LICENSE_REGKEY exists under
' Licenses in HKEY_CLASSES_ROOT and has a default value. At run time, a license is issued without
' any registry check. Both nested license classes report the licensed type's full name as their
' key, and their Dispose does nothing.
Imports System.ComponentModel
Imports Microsoft.Win32

''' <summary>
''' Licenses the component with for usage in design and runtime.
''' </summary>
Friend Class RegistryLicenseProvider : Inherits LicenseProvider

    ''' <summary>
    ''' Used as the subkey name under HKEY_CLASSES_ROOT\Licenses, so installer and provider must
    ''' agree on it.
    ''' </summary>
    Private Const LICENSE_REGKEY As String = "A632F7F6-4534-47DF-98B4-87E590F47BD8" ' The key value does not really matter as long as it is unique 


    ''' <summary>
    ''' With allowExceptions False, a missing key or value yields Nothing rather than an exception.
    ''' </summary>
    Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As License

        Try
            If context.UsageMode = LicenseUsageMode.Designtime Then
                ' The key is opened writable, so lacking write access to it raises an error, which
                ' the Catch turns into a LicenseException.
                Dim licKeyHive As RegistryKey = Registry.ClassesRoot.OpenSubKey("Licenses\" & LICENSE_REGKEY, True)
                If licKeyHive Is Nothing Then
                    If allowExceptions Then
                        Throw New LicenseException(type, instance, "Could not get design-time license for '" & type.FullName & "'")
                    Else
                        Return Nothing
                    End If
                Else
                    ' GetValue("") reads the key's default value; the key existing without it
                    ' still counts as unlicensed.
                    If licKeyHive.GetValue("") Is Nothing Then
                        If allowExceptions Then
                            Throw New LicenseException(type, instance, "Could not get design-time license for: " & type.FullName)
                        Else
                            Return Nothing
                        End If
                    Else
                        Return New RegLicense(Me, type)
                    End If
                End If
            Else
                ' Run time never touches the registry, so deployed machines need no license key.
                Return New RuntimeRegLicense(Me, type)
            End If
        Catch ex As Exception
            ' Every failure, including the LicenseExceptions thrown above, is rethrown here with
            ' this message, even when allowExceptions is False.
            Throw New LicenseException(type, instance, "Unable to get design-time license for '" & type.FullName & "'")
        End Try

    End Function


    Private Class RuntimeRegLicense : Inherits License

        Private LicenseOwner As RegistryLicenseProvider
        Private LicenseType As System.Type

        Public Sub New(ByVal licOwner As RegistryLicenseProvider, ByVal licType As System.Type)
            LicenseOwner = licOwner
            LicenseType = licType
        End Sub

        Public Overrides Sub Dispose()
        End Sub

        Public Overrides ReadOnly Property LicenseKey() As String
            Get
                Return LicenseType.FullName
            End Get
        End Property


    End Class


    Private Class RegLicense : Inherits License

        Private LicenseOwner As RegistryLicenseProvider
        Private LicenseType As System.Type

        Public Sub New(ByVal licOwner As RegistryLicenseProvider, ByVal licType As System.Type)
            LicenseOwner = licOwner
            LicenseType = licType
        End Sub

        Public Overrides Sub Dispose()
        End Sub

        Public Overrides ReadOnly Property LicenseKey() As String
            Get
                Return LicenseType.FullName
            End Get
        End Property


    End Class


End Class
