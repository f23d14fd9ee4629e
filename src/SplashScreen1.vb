Imports System.Media

Public NotInheritable Class SplashScreen1

    Private m_IsAnimating As Boolean
    ''' <summary>
    ''' Shared by PlayGIF and the close handler, because ImageAnimator keeps track of animations per
    ''' image instance.
    ''' </summary>
    Private m_Loader As Image = My.Resources.loader

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Versionlabel.Text = "Versie " + My.Application.Info.Version.ToString
            Me.Refresh()
            ' Repaints and pumps messages so the version text shows before loading continues.
            Application.DoEvents()

            If My.Application.Info.Title <> "" Then

            End If
            Me.Refresh()
            Application.DoEvents()

            PlayGIF()
        Catch ex As Exception
            ' Any failure while loading, including in PlayGIF, is shown as a message box, and the
            ' splash form still opens.
            MsgBox(ex.Message)
        End Try

    End Sub

    Public Property IsAnimating() As Boolean
        Get
            Return m_IsAnimating
        End Get
        Set(ByVal value As Boolean)
            m_IsAnimating = value
        End Set
    End Property

    Private Sub PlayGIF()

        ' The flag makes the loader handler register only once, even if PlayGIF runs again.
        If (Not m_IsAnimating) Then
            ImageAnimator.Animate(m_Loader, New EventHandler(AddressOf OnFrameChanged))
            m_IsAnimating = True
        End If
    End Sub

    ''' <summary>
    ''' ImageAnimator calls this on each frame timer tick, and UpdateFrames moves the loader to its
    ''' current frame for the next paint.
    ''' </summary>
    Private Sub OnFrameChanged(ByVal o As Object, ByVal e As EventArgs)
        If (m_IsAnimating) Then
            ImageAnimator.UpdateFrames()
        End If
    End Sub

    Private Sub SplashScreen1_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' A new delegate to the same method on this form counts as equal, so this removes the
        ' handler that PlayGIF added.
        ImageAnimator.StopAnimate(m_Loader, New EventHandler(AddressOf OnFrameChanged))
    End Sub

End Class
