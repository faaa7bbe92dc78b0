''' <summary>
''' Holds the command-line switches filled by the CommandLine parser: -n/--name is required and
''' gives the application name, -u requests removal instead of registration, and -s suppresses
''' message boxes.
''' </summary>
Public Class Options

    <CommandLine.Option("u"c, "unreg", Required:=False, HelpText:="Entfern die Anwendung aus der Registrierung des ClientService")>
    Public Property UnReg As Boolean

    <CommandLine.Option("n"c, "name", Required:=True, HelpText:="Registriert den übergebenen Anwendungsnamen am ClientService.")>
    Public Property Name As String

    <CommandLine.Option("s"c, "silent", Required:=False, HelpText:="Wenn True, wird das Entfernen der ClientService-Installation ohne Benutzerbestätigung ausgeführt.")>
    Public Property Silent As Boolean

End Class
