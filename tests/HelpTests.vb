Imports System.IO

Public Class HelpTests
    ' ? > Help opens help/init.htm under the program's start-up folder (the folder of App.exe).
    <Fact>
    Sub HelpPageIsBesideTheProgram()
        Dim page = Path.Combine(Path.GetDirectoryName(GetType(Windipoles).Assembly.Location), "help/init.htm")
        Assert.Contains("Print network", File.ReadAllText(page))
    End Sub
End Class
