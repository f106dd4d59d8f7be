Imports System.Web.HttpUtility
Imports System.Web
''' <summary>
''' Declares an empty class with no members or behaviour.
''' </summary>
Class readermodule
End Class
