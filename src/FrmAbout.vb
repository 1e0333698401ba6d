Option Strict Off
Option Explicit On 

Imports System.Drawing.Imaging
Imports System.Windows.Forms

Partial Public Class FrmAbout

    Public Sub New()
        ' The base Form must be built before InitializeComponent creates and adds the controls.
        MyBase.New()

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        'Ajoutez une fonction d'initialisation après l'appel InitializeComponent()

    End Sub

    Private Sub FrmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MyBar.Text = General.regInfoStr

    End Sub


    Private Sub BtnSavePass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
