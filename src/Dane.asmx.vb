Imports System
Imports System.Web
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services

''' <summary>
''' ScriptService lets page script call these methods, and enableSession gives each one the caller's
''' ASP.NET session.
''' </summary>
<System.Web.Services.WebService(Namespace:="JK_WWW_Rezerwacje"), _
    System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1), _
    ToolboxItem(True), _
    ScriptService()> _
Public Class JK_WWW_Rezerwacje
    Inherits System.Web.Services.WebService

#Region "Session"

    <System.Web.Services.WebMethod(enableSession:=True)> _
    Public Function GetSessionValue(Name As String) As String
        Dim ret As String = String.Empty
        ' Yields an empty string when there is no session or nothing is stored under Name;
        ' otherwise it returns the stored object's ToString.
        If Not IsNothing(Session) And Not IsNothing(Session(Name)) Then
            ret = Session(Name).ToString
        End If
        Return ret
    End Function

    <System.Web.Services.WebMethod(enableSession:=True)> _
    Public Sub SetSessionValue(ByVal Name As String, ByVal Value As String)
        Dim ret As String = String.Empty
        ' Without a session the value is dropped silently, so a later GetSessionValue returns an
        ' empty string.
        If Not IsNothing(Session) Then Session(Name) = Value
    End Sub

#End Region

End Class
