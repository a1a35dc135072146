' A plain stand-in for ZwCAD, the CAD program that loads this plug-in; it is not ZwCAD. ZwCAD can't
' be had here, so this holds only the ZwSoft.ZwCAD types and members that the plug-in calls, and,
' as its Sub Main, a short host: it loads the plug-in as NETLOAD would and runs the commands typed
' on standard input.
Imports System.Globalization
Imports System.Reflection

Namespace ZwSoft.ZwCAD.Runtime

    ''' <summary>Marks a plug-in method as the command GlobalName.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly Property GlobalName As String

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class Exception
        Inherits System.Exception
    End Class

End Namespace

Namespace ZwSoft.ZwCAD.ApplicationServices

    Public NotInheritable Class Application

        ' Only the user variables, with the host's defaults; names are matched in any case.
        Private Shared ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Shared Sub New()
            For I As Integer = 1 To 5
                Variables("USERI" & I) = 0
                Variables("USERR" & I) = 0.0
                Variables("USERS" & I) = ""
            Next
        End Sub

        Public Shared ReadOnly Property DocumentManager As New DocumentCollection

        ''' <summary>An unknown name throws, as in the host.</summary>
        Public Shared Function GetSystemVariable(name As String) As Object
            Return Variables(name)
        End Function

        ''' <summary>The value takes the variable's own type: Integer, Double or String.</summary>
        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Variables(name) = Convert.ChangeType(value, Variables(name).GetType(), CultureInfo.InvariantCulture)
        End Sub

    End Class

    Public Class DocumentCollection
        Public ReadOnly Property MdiActiveDocument As New Document
    End Class

    Public Class Document
        ''' <summary>Writes the command to the command line; this stand-in runs no LISP.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            Console.WriteLine(command)
        End Sub
    End Class

End Namespace

Public Module ZwCadHost

    ''' <summary>
    ''' ZwCad.exe plug-in.dll: loads the plug-in, then runs each line of standard input as a command
    ''' until the input ends. "SETVAR name" prints a variable and "SETVAR name value" sets it.
    ''' </summary>
    <STAThread>
    Public Sub Main(args As String())
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each plugInType As Type In Assembly.LoadFrom(args(0)).GetTypes()
            For Each method As MethodInfo In plugInType.GetMethods()
                Dim command = method.GetCustomAttribute(Of ZwSoft.ZwCAD.Runtime.CommandMethodAttribute)()
                If command IsNot Nothing Then commands(command.GlobalName) = method
            Next
        Next

        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim words As String() = line.Trim().Split(New Char() {" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then
                ' A blank line does nothing.
            ElseIf String.Equals(words(0), "SETVAR", StringComparison.OrdinalIgnoreCase) AndAlso words.Length > 1 Then
                If words.Length = 2 Then
                    Console.WriteLine(Convert.ToString(ZwSoft.ZwCAD.ApplicationServices.Application.GetSystemVariable(words(1)), CultureInfo.InvariantCulture))
                Else
                    ZwSoft.ZwCAD.ApplicationServices.Application.SetSystemVariable(words(1), words(2))
                End If
            ElseIf commands.ContainsKey(words(0)) Then
                Dim method As MethodInfo = commands(words(0))
                method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
            Else
                Console.WriteLine("Unknown command """ & words(0) & """.")
            End If
            line = Console.ReadLine()
        Loop
    End Sub

End Module
