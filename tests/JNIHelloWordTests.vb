' Each test runs the built host, which runs JNIHelloWord.main in a Java VM, and reads what it prints.
Imports Xunit

Public Class JNIHelloWordTests
    Private Shared Function Run(ByVal args As String) As String()
        Using p = Process.Start(New ProcessStartInfo(IO.Path.Combine(AppContext.BaseDirectory, "JNIHelloWordHost"), args) With {.RedirectStandardOutput = True, .RedirectStandardError = True})
            Return (p.StandardOutput.ReadToEnd() & p.StandardError.ReadToEnd()).Split(vbLf)
        End Using
    End Function

    ' One row per native, in the order of JNIHelloWord.main.
    <Theory>
    <InlineData("1 a", "VB-PrintMessage")>
    <InlineData("42 a", "PrintMessage(42) = 42")>
    <InlineData("3 tea", "PrintMessage(tea, 3) = tea")>
    <InlineData("3 tea", "PrintMessage(tea, 3L) = tea")>
    <InlineData("1 a", "PrintMessageStatic() = VB-PrintMessageStatic")>
    <InlineData("1 a", "VB-PrintMessageStatic(int)")>
    <InlineData("1 tea", "tea", "PrintMessageStatic(tea) = 110")>
    Public Sub NativePrintsExpectedLines(ByVal args As String, ByVal ParamArray lines As String())
        Dim output = Run(args)
        For Each line In lines
            Assert.Contains(line, output)
        Next
    End Sub

    <Fact>
    Public Sub DotNetExceptionReachesJavaAsRuntimeException()
        ' With no text, PrintMessageStatic(String) gets null, and its conversion to a .NET String throws.
        Assert.Contains("Exception in thread ""main"" java.lang.RuntimeException: Exception in Native Code", Run("1"))
    End Sub
End Class
