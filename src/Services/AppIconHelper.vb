Imports System.Drawing
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

Namespace Services
	Public NotInheritable Class AppIconHelper

		Private Sub New()
		End Sub

		Private Shared _cachedIcon As Icon
		Private Shared ReadOnly IconLock As New Object()

		''' <summary>
		''' Every caller receives the same cached Icon instance, so callers should not dispose it.
		''' </summary>
		Public Shared Function LoadAppIcon() As Icon
			' The lock keeps concurrent first calls from loading the icon twice.
			SyncLock IconLock
				' A Nothing result is not remembered, so a failed load is retried on every call.
				If _cachedIcon Is Nothing Then
					_cachedIcon = LoadAppIconCore()
				End If
				Return _cachedIcon
			End SyncLock
		End Function

		Private Shared Function LoadAppIconCore() As Icon
			' 1) Prefer an embedded icon resource so the exact same file used for the EXE also drives
			'    the DevExpress form icons.
			Try
				Dim asm As Assembly = Assembly.GetExecutingAssembly()

				Dim resourceNames() As String = asm.GetManifestResourceNames()

				' Try to find any *.app.ico resource – the default app.ico produces "<Namespace>.app.ico".
				Dim iconResourceName As String = resourceNames.FirstOrDefault(Function(n) n.EndsWith(".app.ico", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(n, "app.ico", StringComparison.OrdinalIgnoreCase))

				If Not String.IsNullOrEmpty(iconResourceName) Then
					Using stream As Stream = asm.GetManifestResourceStream(iconResourceName)
						If stream IsNot Nothing Then
							Return New Icon(stream)
						End If
					End Using
				End If
			Catch
				' Ignore any failure and fall back to the executable icon or null.
			End Try

			' 2) Fallback: try to use the EXE's own icon (if it has one).
			Try
				Dim exePath As String = System.Windows.Forms.Application.ExecutablePath
				If Not String.IsNullOrEmpty(exePath) AndAlso File.Exists(exePath) Then
					Return Icon.ExtractAssociatedIcon(exePath)
				End If
			Catch
			End Try

			' Reached when neither source yields an icon; callers must handle Nothing.
			Return Nothing
		End Function
	End Class
End Namespace
