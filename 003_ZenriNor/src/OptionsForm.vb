' Declares, as fields of a partial Form class, the controls of an options dialog: Apply, OK and
' Cancel buttons, a tab control with its pages, and the text boxes, check boxes, radio buttons,
' time pickers, list and grid that hold each setting. The DesignerGenerated attribute marks the
' class for the Windows Forms designer. Because the class is partial, these fields join the other
' parts of OptionsForm at compile time. Every control is declared Friend WithEvents, so any part
' of the class can bind to its events with Handles clauses.
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class OptionsForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new control to one of these fields moves every Handles binding
    ''' from the old control to the new one, so replacing a field's value at run time also rewires
    ''' its handlers.
    ''' </summary>
    Friend WithEvents btnApply As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    ''' <summary>
    ''' The tab pages are separate fields, and nothing here sets their order or parent. Adding them
    ''' to the TabControl's TabPages collection decides that.
    ''' </summary>
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPageGeneral As TabPage
    Friend WithEvents Label32 As Label
    Friend WithEvents Label31 As Label
    Friend WithEvents Label30 As Label
    Friend WithEvents cbShowSystemTray As CheckBox
    Friend WithEvents PictureBox6 As PictureBox
    Friend WithEvents txtUploadDomainName As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents Label13 As Label
    Friend WithEvents dtStopTime As DateTimePicker
    Friend WithEvents dtStartTime As DateTimePicker
    Friend WithEvents Label3 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents txtUploadPassword As TextBox
    Friend WithEvents txtUploadUsername As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label28 As Label
    Friend WithEvents Label29 As Label
    Friend WithEvents TabPageAdvanced As TabPage
    ''' <summary>
    ''' RadioButtons that share one parent container exclude each other automatically, so each pair
    ''' only acts as a choice if both sit in the same panel or page.
    ''' </summary>
    Friend WithEvents rbUploadBetween As RadioButton
    Friend WithEvents rbUploadAnytime As RadioButton
    Friend WithEvents TabPageNetwork As TabPage
    Friend WithEvents AdaptersCheckedListBox As CheckedListBox
    Friend WithEvents rbAdaptersOnlySelectedRecord As RadioButton
    Friend WithEvents rbAdaptersAllRecord As RadioButton
    Friend WithEvents PictureBox9 As PictureBox
    Friend WithEvents Label39 As Label
    Friend WithEvents Label40 As Label
    Friend WithEvents lnkPacketFilterHelp As LinkLabel
    Friend WithEvents Label53 As Label
    Friend WithEvents txtNetworkPacketFilter As TextBox
    Friend WithEvents Label52 As Label
    Friend WithEvents txtLocation As TextBox
    Friend WithEvents Label57 As Label
    Friend WithEvents Label56 As Label
    Friend WithEvents Label55 As Label
    Friend WithEvents Label54 As Label
    Friend WithEvents PictureBox13 As PictureBox
    Friend WithEvents Label58 As Label
    Friend WithEvents cbIncludeIncompleteCallsInTotal As CheckBox
    Friend WithEvents TabPageArchive As TabPage
    Friend WithEvents Label63 As Label
    Friend WithEvents btnArchiveLocalPathChange As Button
    Friend WithEvents txtArchiveLocalPath As TextBox
    Friend WithEvents btnArchiveLocalPathEnabled As RadioButton
    Friend WithEvents txtSIPRECTLSCertificatePfxPassword As TextBox
    Friend WithEvents Label51 As Label
    Friend WithEvents Label59 As Label
    Friend WithEvents Label60 As Label
    Friend WithEvents Panel5 As Panel
    Friend WithEvents txtSIPRECTLSPort As TextBox
    Friend WithEvents rbSIPRECTLSPortYes As RadioButton
    Friend WithEvents rbSIPRECTLSPortNo As RadioButton
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents MitelSRCPort As TextBox
    Friend WithEvents MitelSRCIPAddress As TextBox
    Friend WithEvents Label68 As Label
    Friend WithEvents MitelTunnelPort As TextBox
    Friend WithEvents MitelTunnelIPAddress As TextBox
    Friend WithEvents Label67 As Label
    Friend WithEvents OIGAddress As TextBox
    Friend WithEvents ICPAddress As TextBox
    Friend WithEvents Label69 As Label
    Friend WithEvents Version As TextBox
    Friend WithEvents LocalPassword As TextBox
    ''' <summary>
    ''' Inside this class, the name CompanyName refers to this text box rather than the inherited
    ''' Control.CompanyName property.
    ''' </summary>
    Friend WithEvents CompanyName As TextBox
    Friend WithEvents ApplicationPassword As TextBox
    Friend WithEvents ApplicationName As TextBox
    Friend WithEvents EventHandlerUrl As TextBox
    Friend WithEvents Label82 As Label
    Friend WithEvents Label81 As Label
    Friend WithEvents Label80 As Label
    Friend WithEvents Label79 As Label
    Friend WithEvents Label74 As Label
    Friend WithEvents Label72 As Label
    Friend WithEvents Label71 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label61 As Label
    Friend WithEvents Label70 As Label
    Friend WithEvents btnAddRemoteServer As Button
    ''' <summary>
    ''' Clicks on the Edit and Delete button columns are raised by the grid, through
    ''' CellContentClick or CellClick, not by the column fields. The event's column index tells the
    ''' two apart.
    ''' </summary>
    Friend WithEvents gridRemoteConnections As DataGridView
    Friend WithEvents Edit As DataGridViewButtonColumn
    Friend WithEvents Delete As DataGridViewButtonColumn
    Friend WithEvents Server As DataGridViewTextBoxColumn
    Friend WithEvents Username As DataGridViewTextBoxColumn
    Friend WithEvents Password As DataGridViewTextBoxColumn
    Friend WithEvents PrivateKey As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Despite its prefix, this is a CheckBox, so it toggles on its own and is not grouped with any
    ''' radio button.
    ''' </summary>
    Friend WithEvents rbIsAdvancedHandler As CheckBox


End Class
