Imports System.Drawing.Drawing2D
Imports DranoNia.Access
Imports System.Runtime.CompilerServices
Imports DranoNia.DataGridViewControl.LanguageManagement
Imports DranoNia.SqlServer
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives


Partial Public Class DataGridViewControl
    Inherits System.Windows.Forms.UserControl

End Class
