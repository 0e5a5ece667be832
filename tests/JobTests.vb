Imports System.IO
Imports Xunit

Public Class JobTests
	''' <summary>
	''' Four levels up from the test output folder; the trailing separator lets later paths be
	''' appended directly.
	''' </summary>
	Private Shared ReadOnly Root As String = Path.GetFullPath(AppContext.BaseDirectory & "../../../../")
	Private Const NotFit As String = "This device driver doesn't correspond to your computer."
	Private Const NotFitJa As String = "このデバイスドライバは、お使いのコンピュータに対応していません。"

	' Runs DDInst on the Windows stand-in, in stubs/ or another folder; returns the first line it prints.
	Private Shared Function Run(system As String, arch As String, Optional wow As String = Nothing,
	                            Optional lang As String = "C", Optional dir As String = "stubs") As String
		Dim psi As New ProcessStartInfo("mono", $"""{Root}stubs/Windows/bin/Debug/net48/Windows.exe"" {system} ""{Root}src/bin/Debug/net48/DDInst.exe""") With {
			.WorkingDirectory = Root & dir, .RedirectStandardOutput = True}
		psi.Environment("PROCESSOR_ARCHITECTURE") = arch
		' Holding AMD64 or similar with x86 above models a 32-bit process on 64-bit Windows.
		psi.Environment("PROCESSOR_ARCHITEW6432") = wow
		psi.Environment("LANG") = lang
		Using p = Process.Start(psi)
			Dim line = p.StandardOutput.ReadLineAsync()
			' If no line comes within 30 seconds, the process is killed.
			line.Wait(30000)
			If Not p.HasExited Then p.Kill()
			Return line.Result
		End Using
	End Function

	<Fact>
	Public Sub ThirtyTwoBitWindowsStartsDpinst()
		Assert.StartsWith("dpinst.exe ran in ", Run("Win32NT 5.1", "x86"))
	End Sub

	<Fact>
	Public Sub SixtyFourBitWindowsStartsDpinst64()
		Assert.StartsWith("dpinst64.exe ran in ", Run("Win32NT 10.0", "AMD64"))
		Assert.StartsWith("dpinst64.exe ran in ", Run("Win32NT 10.0", "x86", "AMD64"))
	End Sub

	<Fact>
	Public Sub UnfitSystemsAreTold()
		Assert.Equal(NotFitJa, Run("Win32Windows 4.10", "x86", lang:="ja_JP.UTF-8"))
		Assert.Equal(NotFit, Run("Win32NT 4.0", "x86"))
		Assert.Equal(NotFit, Run("Win32NT 5.0", "x86"))
		Assert.Equal(NotFitJa, Run("Win32NT 10.0", "IA64", lang:="ja_JP.UTF-8"))
		Assert.Equal(NotFit, Run("Win32NT 10.0", "x86", "IA64"))
		Assert.Equal(NotFit, Run("Win32NT 10.0", "ARM64"))
		Assert.Equal(NotFit, Run("Win32NT 10.0", "x86", "ARM64"))
	End Sub

	<Fact>
	Public Sub InstallerThatCannotStartShowsWhy()
		' An empty dir makes the repository root the working folder instead of stubs.
		Assert.Equal("Cannot find the specified file", Run("Win32NT 10.0", "AMD64", dir:=""))
	End Sub
End Class
