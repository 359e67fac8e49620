' Event handlers for eight windows and several of their child controls, each bound through Handles
' clauses and built to one pattern. Every window has a Disposed handler and a FormClosing handler
' that read the window's own Props. When DaOrNet accepts ForbidClose, the close is cancelled. When
' MainForm marks the window as main, the whole application ends. Any other window is only hidden.
' proj.isCLOSING is the shared flag, set before every Application.Exit call. Six text boxes pass
' their key presses through TextBoxAllow, and the browser control forwards new-window requests and
' keeps a last link.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms

Imports VB = Microsoft.VisualBasic
Imports System.ComponentModel
Imports Microsoft.VisualBasic


Partial Module CodeAlg

	'-----------------------------------------------------------------------------------------------------------------
	'EXPLORER0 - EXPLORER0
	Sub EXPLORER0EXPLORER0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EXPLORER0EXPLORER0.Disposed
		' Disposal of a main window also ends the program, so the process does not go on without
		' it even when the form was torn down without a normal close. isCLOSING is raised before
		' Exit, as in FormClosing.
		If DaOrNet(EXPLORER0EXPLORER0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	''' <summary>
	''' Branch order matters: ForbidClose is tested before isCLOSING, so a window with that flag
	''' refuses to close even while an exit is under way. Application.Exit raises FormClosing on
	''' each open form and is held back by that cancel.
	''' </summary>
	Sub EXPLORER0EXPLORER0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles EXPLORER0EXPLORER0.FormClosing
		If DaOrNet(EXPLORER0EXPLORER0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(EXPLORER0EXPLORER0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			' Reached when MainForm matches, ignoring case, the text trans returns for "Да", or
			' when isCLOSING is already set. Hiding first takes the window off screen, isCLOSING lets
			' Exit close the rest, and e.Cancel stays False so this close proceeds.
			EXPLORER0EXPLORER0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			' A non-main window cancels its close and only hides, so the form and its controls
			' stay undisposed. Its Disposed handler does not run from this path, and Show can
			' bring the same instance back.
			e.Cancel = True
			EXPLORER0EXPLORER0.Hide()
		End If
	End Sub
	'EXPLORER0 - Media10
	Sub EXPLORER0Media10_SizeChangedNado(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EXPLORER0Media10.SizeChanged
		' Props.Refresh runs again on every size change, including changes caused by the form's
		' own layout.
		EXPLORER0Media10.Props.Refresh()
	End Sub
	'EXPLORER0 - Web_browser10
	Sub EXPLORER0Web_browser10_StatusTextChangedNado(ByVal sender As Object, ByVal e As System.EventArgs) Handles EXPLORER0Web_browser10.StatusTextChanged
		' sender is typed Object, so StatusText and lastLink are reached late-bound. The empty
		' check keeps a cleared status from overwriting lastLink. The URI test lets relative as
		' well as absolute forms through, so lastLink keeps the most recent accepted text.
		If sender.StatusText <> "" AndAlso System.Uri.IsWellFormedUriString(CStr(sender.StatusText), System.UriKind.RelativeOrAbsolute) Then sender.lastLink = sender.StatusText
	End Sub
	Sub EXPLORER0Web_browser10_NewWindowNado(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles EXPLORER0Web_browser10.NewWindow
		' The same sender and CancelEventArgs are passed on, so any Cancel set by the shared
		' handler applies to this browser's new-window request.
		WebBrowser_NewWindowNado(sender, e)
	End Sub
	'EXPLORER0 - Text10
	Sub EXPLORER0Text10_KeyPressNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EXPLORER0Text10.KeyPress
		' TextBoxAllow's result becomes Handled, and a True value drops the keystroke before the
		' text box takes it.
		e.Handled = TextBoxAllow(sender, e)
	End Sub
	'EXPLORER0 - Text20
	Sub EXPLORER0Text20_KeyPressNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EXPLORER0Text20.KeyPress
		' Uses the same key filter as Text10, applied through the shared helper so the rule stays
		' in one place.
		e.Handled = TextBoxAllow(sender, e)
	End Sub
	'EXPLORER0 - Text30
	Sub EXPLORER0Text30_KeyPressNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EXPLORER0Text30.KeyPress
		e.Handled = TextBoxAllow(sender, e)
	End Sub

	'EDIT0 - EDIT0
	Sub EDIT0EDIT0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EDIT0EDIT0.Disposed
		' Mirrors the explorer window's Disposed rule, but reads EDIT0's own MainForm value, so
		' each window is marked main on its own.
		If DaOrNet(EDIT0EDIT0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	''' <summary>
	''' Uses the same three-way close rule, read from this window's Props, so EDIT0 can be
	''' unclosable, main or merely hidden regardless of the other windows.
	''' </summary>
	Sub EDIT0EDIT0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles EDIT0EDIT0.FormClosing
		If DaOrNet(EDIT0EDIT0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(EDIT0EDIT0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			EDIT0EDIT0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			e.Cancel = True
			EDIT0EDIT0.Hide()
		End If
	End Sub
	'EDIT0 - Text10
	Sub EDIT0Text10_KeyPressNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EDIT0Text10.KeyPress
		' Filters keys through the same helper as the explorer text boxes.
		e.Handled = TextBoxAllow(sender, e)
	End Sub

	'ASCIIEDIT0 - ASCIIEDIT0
	Sub ASCIIEDIT0ASCIIEDIT0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ASCIIEDIT0ASCIIEDIT0.Disposed
		If DaOrNet(ASCIIEDIT0ASCIIEDIT0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	''' <summary>
	''' Whether an exit is already running depends only on the shared isCLOSING flag. A close of
	''' this window during shutdown therefore takes the exit branch even when its own MainForm is
	''' not set.
	''' </summary>
	Sub ASCIIEDIT0ASCIIEDIT0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles ASCIIEDIT0ASCIIEDIT0.FormClosing
		If DaOrNet(ASCIIEDIT0ASCIIEDIT0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(ASCIIEDIT0ASCIIEDIT0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			ASCIIEDIT0ASCIIEDIT0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			e.Cancel = True
			ASCIIEDIT0ASCIIEDIT0.Hide()
		End If
	End Sub
	'ASCIIEDIT0 - Text10
	Sub ASCIIEDIT0Text10_KeyPressNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ASCIIEDIT0Text10.KeyPress
		' Uses the same key filter as the other text boxes.
		e.Handled = TextBoxAllow(sender, e)
	End Sub

	'LIST0 - LIST0
	Sub LIST0LIST0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LIST0LIST0.Disposed
		If DaOrNet(LIST0LIST0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	''' <summary>
	''' Closing this window applies the same rule. Because Exit runs from inside this handler, the
	''' remaining windows receive their FormClosing while isCLOSING is already True.
	''' </summary>
	Sub LIST0LIST0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles LIST0LIST0.FormClosing
		If DaOrNet(LIST0LIST0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(LIST0LIST0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			LIST0LIST0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			e.Cancel = True
			LIST0LIST0.Hide()
		End If
	End Sub
	'LIST0 - Text10
	Sub LIST0Text10_KeyPressNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LIST0Text10.KeyPress
		e.Handled = TextBoxAllow(sender, e)
	End Sub

	'TABLE0 - TABLE0
	Sub TABLE0TABLE0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TABLE0TABLE0.Disposed
		If DaOrNet(TABLE0TABLE0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	''' <summary>
	''' This window has only the close and dispose handlers; none of its controls are wired here.
	''' </summary>
	Sub TABLE0TABLE0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles TABLE0TABLE0.FormClosing
		If DaOrNet(TABLE0TABLE0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(TABLE0TABLE0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			TABLE0TABLE0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			e.Cancel = True
			TABLE0TABLE0.Hide()
		End If
	End Sub

	'STORE0 - STORE0
	Sub STORE0STORE0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles STORE0STORE0.Disposed
		If DaOrNet(STORE0STORE0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	Sub STORE0STORE0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles STORE0STORE0.FormClosing
		If DaOrNet(STORE0STORE0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(STORE0STORE0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			' Hide comes before Exit, so the window leaves the screen even if another form's
			' ForbidClose stops the exit.
			STORE0STORE0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			e.Cancel = True
			STORE0STORE0.Hide()
		End If
	End Sub

	'INVENTORY0 - INVENTORY0
	Sub INVENTORY0INVENTORY0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles INVENTORY0INVENTORY0.Disposed
		If DaOrNet(INVENTORY0INVENTORY0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	Sub INVENTORY0INVENTORY0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles INVENTORY0INVENTORY0.FormClosing
		If DaOrNet(INVENTORY0INVENTORY0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(INVENTORY0INVENTORY0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			INVENTORY0INVENTORY0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			' A plain close leaves isCLOSING untouched, so a later close of a main window still
			' follows the normal path.
			e.Cancel = True
			INVENTORY0INVENTORY0.Hide()
		End If
	End Sub

	'_Useful_objects0 - _Useful_objects0
	Sub _Useful_objects0_Useful_objects0_DisposedEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _Useful_objects0_Useful_objects0.Disposed
		If DaOrNet(_Useful_objects0_Useful_objects0.Props.MainForm) = True Then
			proj.isCLOSING = True
			Application.Exit()
		End If
	End Sub
	''' <summary>
	''' This is the last window with the identical pair of handlers. Any change to the close rule
	''' has to be repeated in each of the eight FormClosing handlers.
	''' </summary>
	Sub _Useful_objects0_Useful_objects0_FormClosingNado(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles _Useful_objects0_Useful_objects0.FormClosing
		If DaOrNet(_Useful_objects0_Useful_objects0.Props.ForbidClose) = True Then
			e.Cancel = True
		ElseIf UCase(_Useful_objects0_Useful_objects0.Props.MainForm) = UCase(trans("Да", False, False, False, False)) Or proj.isCLOSING Then
			_Useful_objects0_Useful_objects0.Hide()
			proj.isCLOSING = True
			Application.Exit()
		Else
			e.Cancel = True
			_Useful_objects0_Useful_objects0.Hide()
		End If
	End Sub
End Module
