Imports System.IO

Public Class HelpTests
    ' ? > Help opens help/init.htm under the program's start-up folder, the folder of App.exe (CodeBase: not the shadow copy).
    <Fact>
    Sub HelpPageIsBesideTheProgram()
        Dim page = Path.Combine(Path.GetDirectoryName(New Uri(GetType(WinDipoles.Windipoles).Assembly.CodeBase).LocalPath), "help/init.htm")
        Assert.Contains("Print network", File.ReadAllText(page))
    End Sub
End Class
