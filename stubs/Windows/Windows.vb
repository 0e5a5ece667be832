' Stand-in for Windows: runs DDInst's Main while Environment.OSVersion says PLATFORM VERSION, and prints
' each message box's text. Usage: Windows.exe PLATFORM VERSION DDInst.exe
Imports System.Reflection
Imports System.Windows.Forms

Module Windows
	Private ReadOnly Os As FieldInfo = GetType(Environment).GetField("os", BindingFlags.NonPublic Or BindingFlags.Static)
	Private ReadOnly Real As OperatingSystem = Environment.OSVersion

	Public Sub Main(args As String())
		Console.OutputEncoding = New Text.UTF8Encoding()
		Os.SetValue(Nothing, New OperatingSystem([Enum].Parse(GetType(PlatformID), args(0)), New Version(args(1))))
		AddHandler AppDomain.CurrentDomain.AssemblyLoad,
			Sub(sender, e) If e.LoadedAssembly.GetName().Name = "System.Windows.Forms" Then Watch()
		Assembly.LoadFrom(args(2)).EntryPoint.Invoke(Nothing, Nothing)
	End Sub

	' Mono's Windows Forms draws only on the true platform.
	Private Sub Watch()
		Os.SetValue(Nothing, Real)
		Dim t As New Timer With {.Interval = 100, .Enabled = True}
		AddHandler t.Tick, Sub()
			For Each f As Form In Application.OpenForms
				Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
				If text IsNot Nothing Then t.Stop() : Console.WriteLine(text.GetValue(f))
			Next
		End Sub
	End Sub
End Module
