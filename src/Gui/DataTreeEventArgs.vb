Imports System.Data

Namespace Gui
	''' <summary>
	''' Holds information about the event that occured on the treeview.
	''' </summary>
	''' <remarks>Use this to create an analog to TreeView.BeforeLabelEditEventHandler
	''' and TreeView.BeforeLabelEditEventArgs</remarks>
	Public Class DataTreeEventArgs
		Inherits EventArgs

		''' <summary>
		''' With the parameterless constructor, the table stays Nothing and the edit type holds the
		''' enum's zero value.
		''' </summary>
		Private m_Table As DataTable
		Private m_Type As DataTreeView.EditType

		''' <summary>
		''' Constructor.
		''' </summary>
		Public Sub New()

		End Sub

		''' <summary>
		''' Constructor. Gives the new arguments.
		''' </summary>
		''' <param name="e">The edit type</param>
		''' <param name="Table">The table</param>
		Public Sub New(e As DataTreeView.EditType, Table As DataTable)
			' Both values are stored as given, with no check, so Table may be Nothing.
			m_Type = e
			m_Table = Table
		End Sub

		''' <summary>
		''' Gets/Sets the type of editing that is done in the
		''' editing of the tree.
		''' </summary>
		Public Property Edit() As DataTreeView.EditType
			Get
				Return m_Type
			End Get
			Set(value As DataTreeView.EditType)
				m_Type = value
			End Set
		End Property

		''' <summary>
		''' Gets/Sets the data table instance.
		''' </summary>
		Public Property Table() As DataTable
			Get
				Return m_Table
			End Get
			Set(value As DataTable)
				' This setter lets a handler replace the table after construction.
				m_Table = value
			End Set
		End Property
	End Class
End Namespace
