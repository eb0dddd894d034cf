Imports System.Net.Http

''' <summary>
''' Calls the page over HTTP as the desk's browser does. INS_URL is the page's address, set by
''' run.sh test.
''' </summary>
Public Module Page

    Private ReadOnly Client As New HttpClient()

    ''' <summary>
    ''' The body of a GET for the action with the given arguments, as name=value pairs.
    ''' </summary>
    Public Function Ask(ByVal type As String, ByVal ParamArray args() As String) As String
        Dim query = "Type=" & type & String.Concat(args.Select(Function(a) "&" & Uri.EscapeDataString(a.Split("="c)(0)) & "=" & Uri.EscapeDataString(a.Substring(a.IndexOf("="c) + 1))))
        Return Client.GetStringAsync(Environment.GetEnvironmentVariable("INS_URL") & "?" & query).Result
    End Function

    ''' <summary>
    ''' The table row (from one "&lt;tr&gt;" to the next) that holds the text.
    ''' </summary>
    Public Function RowOf(ByVal body As String, ByVal text As String) As String
        Return body.Split({"<tr>"}, StringSplitOptions.None).Single(Function(r) r.Contains(text))
    End Function

End Module
