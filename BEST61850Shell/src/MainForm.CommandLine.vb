' Declares, within the main form class, a delegate type for methods that receive the command-line
' arguments as a read-only string collection.
Imports System.Collections.ObjectModel
Imports System.Security.Permissions
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList

Imports Basler.BEST61850.Logic
Imports Basler.BEST61850.Interface
Imports DevExpress.XtraBars

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Handlers get the commands as passed and cannot add, remove or replace entries through this
  ''' collection.
  ''' </summary>
  Public Delegate Sub ProcessCommandLineDelegate(ByVal Commands As ReadOnlyCollection(Of String))

End Class
