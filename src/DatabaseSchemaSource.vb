' Reads the two embedded XML schema resources from this assembly and returns each one whole as a
' string.
Imports System.IO
Imports System.Reflection

Public MustInherit Class DatabaseSchemaSource
    ''' <summary>
    ''' A private constructor on a MustInherit class means no instance or outside subclass can
    ''' exist, so only the shared functions are used.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function GetPcsDatabaseSchemaXml() As String
        Dim strResult As String
        ' If the resource name does not match, GetManifestResourceStream returns Nothing and the
        ' StreamReader constructor throws.
        Using strmResource As Stream = GetType(DatabaseSchemaSource).Assembly.GetManifestResourceStream("Valtatia.SMSOrders.PCSSchema.xml")
            Using strmReader As New StreamReader(strmResource)
                strResult = strmReader.ReadToEnd
            End Using
        End Using
        Return strResult
    End Function

    Public Shared Function GetSmsDatabaseSchemaXml() As String
        Dim strResult As String
        Using strmResource As Stream = GetType(DatabaseSchemaSource).Assembly.GetManifestResourceStream("Valtatia.SMSOrders.SMSSchema.xml")
            Using strmReader As New StreamReader(strmResource)
                strResult = strmReader.ReadToEnd
            End Using
        End Using
        Return strResult
    End Function
End Class
