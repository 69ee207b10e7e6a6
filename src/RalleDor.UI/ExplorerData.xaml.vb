Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Xps
Imports System.Windows.Xps.Serialization
Imports System.Windows.Xps.Packaging

Imports System.Printing
Imports System.Printing.Interop



Imports RalleDor.DataModel
Imports RalleDor.Documents

Imports Ionic.Zip

Partial Public Class ExplorerData

    Inherits UserControl

End Class
