Imports System.Windows
Imports System.Windows.Controls

Public Class ucOverview
    Public Event StatusChanged(ByVal sender As Object, ByVal Status As modCommon.eCheckStatus)
    ''' <summary>
    ''' m_Status starts as Unverified. Load puts it back there, and only the checkbox handler moves
    ''' it to Verified or Corrected.
    ''' </summary>
    Private m_Status As modCommon.eCheckStatus = modCommon.eCheckStatus.Unverified

    Public ReadOnly Property Status()
        Get
            Return m_Status
        End Get
    End Property

    ''' <summary>
    ''' The three opening fragments differ only in background colour. ReLoad picks one to match
    ''' m_Status and closes it with "&lt;/p&gt;&lt;/body&gt;".
    ''' </summary>
    Private Const cUnverified As String = "<body style=""background-color:LightYellow; font-size:14px;""><p> "
    Private Const cVerified As String = "<body style=""font-size:14px; background-color:#EFFFEF;""><p>"
    Private Const cCorrected As String = "<body style=""font-size:14px; background-color:#FFF4F6;""><p>"
    Private m_Para As String

    ''' <summary>
    ''' Rebuilds the whole page from the Overview element of g_SelectedProfile each time it runs.
    ''' Every status change calls it so the page colour follows the checkbox.
    ''' </summary>
    Private Sub ReLoad()
        Try
            Select Case m_Status
                Case modCommon.eCheckStatus.Unverified
                    m_Para = cUnverified

                Case modCommon.eCheckStatus.Verified
                    m_Para = cVerified

                Case modCommon.eCheckStatus.Corrected
                    m_Para = cCorrected
            End Select

            ' HtmlEncode escapes everything, and the next line turns &lt; and &gt; back into tags,
            ' so markup stored in the text still renders. Line feeds become breaks, so "a<b>x</b>"
            ' + LF + "c" renders as a bold x followed by a new line.
            Dim s As String = Web.HttpUtility.HtmlEncode(ValueOrEmpty(g_SelectedProfile.Element("Overview")))
            s = s.Replace("&lt;", "<").Replace("&gt;", ">").Replace(vbLf, "<br>").Replace("’", "&#8217")
            ' Typographic characters are swapped for HTML entities before the string goes to
            ' NavigateToString.
            s = s.Replace("„", "&bdquo;").Replace(Chr(147), "&ldquo;").Replace("—", "&mdash;").Replace("–", "&ndash;")
            s = s.Replace("•", "&bull;").Replace("™", "&trade;").Replace("†", "&dagger;").Replace("‰", "&permil;")
            wbOverview.NavigateToString(m_Para & s & "</p></body>")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the control for a newly chosen profile. StatusChanged is raised before rendering so
    ''' subscribers see Unverified straight away.
    ''' </summary>
    Public Sub Load()
        m_Status = modCommon.eCheckStatus.Unverified
        chkOK.IsChecked = False
        dp2Main.Background = FindResource("UnverifiedBackground")
        RaiseEvent StatusChanged(Me, m_Status)
        ReLoad()
    End Sub

    ''' <summary>
    ''' Only the left button toggles; other buttons fall through unhandled. Setting e.Handled keeps
    ''' the CheckBox's own mouse handling from toggling it a second time.
    ''' </summary>
    Private Sub chkOK_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles chkOK.PreviewMouseDown

        If e.ChangedButton = Input.MouseButton.Left Then
            ' IsChecked is a nullable Boolean, so both Nothing and False become True here, and
            ' True becomes False.
            chkOK.IsChecked = If(chkOK.IsChecked, False, True)

            ' Checked means Verified and unchecked means Corrected. This handler never returns the
            ' status to Unverified; only Load does that.
            If chkOK.IsChecked Then
                m_Status = modCommon.eCheckStatus.Verified
                dp2Main.Background = FindResource("VerifiedBackground")
                Call ReLoad()
            Else
                m_Status = modCommon.eCheckStatus.Corrected
                dp2Main.Background = FindResource("CorrectedBackground")
                Call ReLoad()
            End If

            RaiseEvent StatusChanged(Me, m_Status)
            e.Handled = True
        End If
    End Sub
End Class
