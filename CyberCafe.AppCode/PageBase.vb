Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Globalization
Imports System.Threading
Imports System.Web.UI

''' <summary>
''' Base class for the site's pages. It sets the culture for each request, logs unhandled page
''' errors and data-binds before rendering.
''' </summary>
Public Class PageBase
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The language comes from the application Cache entry "Culture" and falls back to bg-BG.
    ''' Decimal and date/time separators and patterns are copied from the thread's existing culture,
    ''' so only language-dependent text changes.
    ''' </summary>
    Protected Overrides Sub InitializeCulture()
        Dim culture As String = TryCast(Cache("Culture"), String)
        If culture Is Nothing Then culture = "bg-BG"
        Dim myClone As CultureInfo = New CultureInfo(culture)
        myClone.NumberFormat.NumberDecimalSeparator = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        myClone.NumberFormat.CurrencyDecimalSeparator = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
        myClone.DateTimeFormat.DateSeparator = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator
        myClone.DateTimeFormat.ShortDatePattern = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern
        myClone.DateTimeFormat.LongDatePattern = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongDatePattern
        myClone.DateTimeFormat.TimeSeparator = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.TimeSeparator
        myClone.DateTimeFormat.ShortTimePattern = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern
        myClone.DateTimeFormat.LongTimePattern = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongTimePattern
        Thread.CurrentThread.CurrentCulture = myClone
        Thread.CurrentThread.CurrentUICulture = myClone
        MyBase.InitializeCulture()
    End Sub

    Protected Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Error
        ' Only logs. The error is not cleared, so the normal error handling still runs.
        Common.LogError(Server.GetLastError)
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Evaluates all data-binding expressions on the page on every request, just before
        ' rendering.
        Me.DataBind()
    End Sub

End Class
