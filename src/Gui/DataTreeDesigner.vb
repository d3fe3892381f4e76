#Region "Imports"
Imports System
Imports System.Windows.Forms
Imports System.ComponentModel.Design
#End Region

Namespace Gui
	''' <summary>
	''' Contains changes specific to the appearance of a DataTreeView control in design view.
	''' </summary>
	Public Class DataTreeDesigner
		Inherits System.Windows.Forms.Design.ControlDesigner

		''' <summary>
		''' Called before property filtering. The base designer shadows the control's own
		''' properties, such as Visible and Enabled, so that they do not act on the design surface.
		''' </summary>
		''' <param name="properties">A dictionary of properties.</param>
		Protected Overrides Sub PreFilterProperties( ByVal properties As System.Collections.IDictionary)
			MyBase.PreFilterProperties(properties)
		End Sub

		''' <summary>
		''' Removes unwanted properties during property filtering.
		''' </summary>
		''' <param name="properties">A dictionary of properties (you have access to the "Nodes"
		''' property of DataTreeView through dictionary["Nodes"]).</param>
		Protected Overrides Sub PostFilterProperties( ByVal properties As System.Collections.IDictionary)
			' Removing the entry hides Nodes from the property list shown in the designer.
			' IDictionary.Remove does nothing when the key is absent, so no check is needed first.
			properties.Remove("Nodes")
		End Sub

	End Class

End Namespace
