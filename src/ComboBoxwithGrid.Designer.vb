Partial Class ComboBoxWithGrid
    Inherits System.Windows.Forms.TextBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
