' Declares the designer-built controls of the initialize form with two product ID constants, an
' event-raising reader object, an EPC string and a feature flag, and disposes the component
' container when the form is disposed.
Imports NorthernApex.RFID.ThingMagic
Imports NorthernApex.RFID.EPCglobal
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmInitialize
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer
    Friend WithEvents optionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents primaryButton As System.Windows.Forms.Button
    Friend WithEvents resultListBox As System.Windows.Forms.ListBox
    Friend WithEvents secondaryTimer As System.Windows.Forms.Timer
    Friend WithEvents countUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents selectionComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents tertiaryButton As System.Windows.Forms.Button
    Friend WithEvents maskedInputBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents secondaryCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents secondaryMaskedBox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents thirdCheckBox As System.Windows.Forms.CheckBox

    Public Const GEMINI_UHF_PID As UInt32 = &H403A629
    Public Const M6e_DevKit_PID As UInt32 = &H403A62A
    ''' <summary>
    ''' The reader is built by the field initializer, so it exists before the constructor body runs.
    ''' </summary>
    Private WithEvents Reader As New M5eControl
    Private _epcValue As String = ""
    Private _featureEnabled As Boolean

    Public Sub New()
        ' The flag is read before InitializeComponent, so it is already set when the controls are
        ' created; any nonzero value counts as True.
        _featureEnabled = (Holders.BlobReader.ReadInt32(4328) <> 0)
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is disposed only on an explicit Dispose call and only if the designer
            ' created it.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Finally runs the base disposal even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
