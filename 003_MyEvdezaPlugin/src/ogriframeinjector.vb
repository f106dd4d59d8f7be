Imports System.Web
Imports Jayrock
Imports Jayrock.Json.Conversion




''' <summary>
''' Holds one raw string: parseraw stores it unchanged, and getTopic returns the stored value.
''' </summary>
Class ogriframeinjector

    Private _m_GetRawblock As String

    Public Sub parseraw(ByVal rawblock As String)
        _m_GetRawblock = rawblock
    End Sub
    Public ReadOnly Property getTopic() As String
        Get
            Return Me._m_GetRawblock
        End Get
    End Property

End Class
