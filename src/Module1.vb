' Chooses a driver installer by Windows platform and processor architecture and runs it, or shows
' a "not supported" message in Japanese or English. Main sets OsLang from the UI culture before
' dispatching, because the message routines read it.
Imports System
Imports System.Globalization
Imports System.Threading
Imports Microsoft.VisualBasic.ApplicationServices

Module Module1
	Private OsLang as String
	Public Sub Main()
		Dim culture As CultureInfo
		culture=Thread.CurrentThread.CurrentUICulture
		if culture.Name="ja-JP" or culture.Name="ja" then
			OsLang="Japan"
		else
			OsLang="English"
		end if

		Dim os As OperatingSystem=Environment.OSVersion
		Select case os.Platform
			Case PlatformID.Win32Windows
				OTHERproc()
			Case PlatformID.Win32NT
				' NT versions 4.x and 5.0 get the unsupported message.
				if os.Version.Major = 4 or (os.Version.Major = 5 and os.Version.Minor = 0) then
					OTHERproc()
				else
					Dim env As String
					env=Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")
					' A 32-bit process on 64-bit Windows sees x86 here, so PROCESSOR_ARCHITEW6432
					' supplies the native architecture; an unset variable returns Nothing, which
					' VB treats as equal to "".
					if env = "" or env = "x86" then
						Dim envW6432 As String
						envW6432=Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")
						if envW6432 = "" or envW6432 = "x86" then
							I386proc()
						elseif envW6432 = "AMD64" then
							AMD64proc()
						elseif envW6432 = "IA64" then
							IA64proc()
						else
							OTHERproc()
						end if
					elseif env = "AMD64" then
						AMD64proc()
					elseif env = "IA64" then
						IA64proc()
					else
						OTHERproc()
					end if
				end if
		End Select

	End Sub

	Private Sub I386proc()
		Try
			Dim proc As Process=Process.Start("dpinst.exe")
			' Waits so the program does not exit before the installer finishes.
			proc.WaitForExit
			proc.Close()
			proc.Dispose()
		Catch ex As Exception
			' A failed start shows the error, then End stops the program.
			MsgBox(ex.Message)
			End
		End Try
	End Sub

	Private Sub AMD64proc()
		Try
			Dim proc As Process=Process.Start("dpinst64.exe")
			proc.WaitForExit
			proc.Close()
			proc.Dispose()
		Catch ex As Exception
			MsgBox(ex.Message)
			End
		End Try
	End Sub

	Private Sub IA64proc()
		if OsLang = "Japan" then
			MsgBox("このデバイスドライバは、お使いのコンピュータに対応していません。")
		else
			MsgBox("This device driver doesn't correspond to your computer.")
		end if
	End Sub

	''' <summary>
	''' Platforms other than Win32Windows and Win32NT match no Case and show nothing.
	''' </summary>
	Private Sub OTHERproc()
		if OsLang="Japan" then
			MsgBox("このデバイスドライバは、お使いのコンピュータに対応していません。")
		else
			MsgBox("This device driver doesn't correspond to your computer.")
		end if
	End Sub
End Module
