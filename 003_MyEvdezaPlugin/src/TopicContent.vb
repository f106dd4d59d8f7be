Imports System.Collections.Generic
Imports Jayrock
Imports Jayrock.Json.Conversion
''' <summary>
''' Holds one JSON object parsed with Jayrock and reads named keys from it as typed read-only
''' properties. It starts as an empty object, and setDetails replaces it completely, so every
''' property reflects only the last string imported.
''' </summary>
Public Class TopicContent
    Dim m_Details As IDictionary

    Public Sub New()
        m_Details = New Json.JsonObject
        
    End Sub

    Public Sub setDetails(ByVal details As String)
        m_Details = JsonConvert.Import(GetType(Json.JsonObject), details)
    End Sub

    Public ReadOnly Property userList() As IList
        Get
            Return CType(Me.m_Details.Item("userList"), IList)
        End Get
    End Property

    Public ReadOnly Property redirect() As String
        Get
            Return CType(Me.m_Details.Item("redirect"), String)
        End Get
    End Property

    Public ReadOnly Property result() As String
        Get
            Return CType(Me.m_Details.Item("result"), String)
        End Get
    End Property

    Public ReadOnly Property errorlist() As String
        Get
            Return CType(Me.m_Details.Item("errorlist"), String)
        End Get
    End Property
    Public ReadOnly Property countdetails() As Integer
        Get
            ' An object with exactly two entries reports 1; any other size reports its real count,
            ' so three keys give 3.
            If m_Details.Count = 2 Then
                Return 1
            Else
                Return Me.m_Details.Count
            End If
        End Get
    End Property
    Public ReadOnly Property status() As Integer
        Get
            Return CInt(Me.m_Details.Item("status"))
        End Get
    End Property

End Class
