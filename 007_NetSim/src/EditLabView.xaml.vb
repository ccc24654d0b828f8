Partial Public Class EditLabView
	''' <summary>
	''' No logic beyond loading the lab fields defined in XAML.
	''' </summary>
	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub

End Class
