<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormTSWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents LinkTitleOne As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkTitleTwo As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkTitleThree As System.Windows.Forms.LinkLabel
    Friend WithEvents FlpStepOne As FlowLayoutPanel
    Friend WithEvents linkBrowseIndexConstituents As LinkLabel
    Friend WithEvents linkBrowseList As LinkLabel
    Friend WithEvents FlpStepTwo As FlowLayoutPanel
    Friend WithEvents lnkAdjustDividendWarning As LinkLabel
    Friend WithEvents lnkIntradayWarning As LinkLabel
    Friend WithEvents FlpStepThree As FlowLayoutPanel
    Friend WithEvents ButtonDownUnivers As Button
    Friend WithEvents ButtonUpUnivers As Button
End Class
