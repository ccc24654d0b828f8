Imports System.Collections.ObjectModel
Imports nsEngine
Imports System.ComponentModel
Imports nsEngine.Activation
Partial Public Class About

#Region "Member Variables"
	''' <summary>
	''' Set by the constructor and used only to read the activated products when the texts are
	''' filled in.
	''' </summary>
	Dim mSystemManager As SystemManager
#End Region

#Region "Constructors"

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="pSystemManager"></param>
	Public Sub New(ByRef pSystemManager As nsEngine.SystemManager)
		' This call is required by the designer.
		InitializeComponent()
		' Add any initialization after the InitializeComponent() call.
		mSystemManager = pSystemManager
	End Sub

	''' <summary>
	''' Handles the Loaded event of the window.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub AboutWindow_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
		InitializeComponent()
		SetTextProperties()
	End Sub

#End Region

#Region "Private Methods"

	''' <summary>
	''' Sets the text properties of all the UI elements on the form.
	''' </summary>
	''' <remarks></remarks>
	Private Sub SetTextProperties()
		'Set the version and copyright strings
		Me.versionTextBlock.Text = String.Format(My.Resources.Resources.versionString, My.Application.Info.Version.ToString) & " (" & GetActivatedVersionsText(mSystemManager.ActivationManager.AvailableProducts) & ")"
		' The first year is fixed. The second year comes from the system clock each time the
		' window loads, and the company name comes from the assembly info.
		Me.copyrightTextBlock.Text = String.Format(My.Resources.Resources.copyrightString, "1998", DateTime.Now.Year.ToString(), My.Application.Info.CompanyName.ToString())

		Me.urlTextBlock.Text = My.Settings.HomeUrl

		' Add "About NetSim..."
		Me.descriptionTextBlock.Text = My.Resources.AboutNetSim.ToString()
	End Sub

	''' <summary>
	''' Iterates through a collection of activated products and extracts the IDs of all the
	''' NetSim versions that are activated. If more than one version of NetSim is activated,
	''' only displays the highest version (that is, if both CCNP and CCNA are activated, only "CCNP" should appear.
	''' </summary>
	''' <param name="pProducts"></param>
	''' <returns></returns>
	Private Function GetActivatedVersionsText(ByVal pProducts As IEnumerable(Of Product)) As String
		' Collect every activated SKU, then prune the list so that only the highest tier of each
		' family is left.
		Dim activatedVersions As List(Of String) = New List(Of String)
		For Each currentProduct In pProducts
			activatedVersions.Add(currentProduct.Sku)
		Next
		'Only display the highest level of NetSim activated. If we have CCNP, there is no need to display CCNA or CCENT
		If activatedVersions.Contains(ProductVersionType.CCNP.ToString()) Then
			' CCNP outranks CCNA, CCENT and DEMO. Remove does nothing when the name is absent, so
			' no Contains check is needed for each one.
			activatedVersions.Remove(ProductVersionType.CCNA.ToString())
			activatedVersions.Remove(ProductVersionType.CCENT.ToString())
			activatedVersions.Remove(ProductVersionType.DEMO.ToString())
		ElseIf activatedVersions.Contains(ProductVersionType.CCNA.ToString()) Then
			activatedVersions.Remove(ProductVersionType.CCENT.ToString())
			activatedVersions.Remove(ProductVersionType.DEMO.ToString())
		ElseIf activatedVersions.Contains(ProductVersionType.CCENT.ToString()) Then
			activatedVersions.Remove(ProductVersionType.DEMO.ToString())
		End If

		'Only display the MHE version activated. If MHE-ICND2 is activated (which includes ICND1), there is no reason
		'to show MHE-ICND1.
		If activatedVersions.Contains(ProductVersionType.MheCCNA.ToString()) Then
			' Any MHE edition also hides DEMO, whichever CCNP/CCNA/CCENT tier was kept above.
			activatedVersions.Remove(ProductVersionType.DEMO.ToString())
		ElseIf activatedVersions.Contains(ProductVersionType.MheICND2.ToString()) Then
			activatedVersions.Remove(ProductVersionType.DEMO.ToString())
		ElseIf activatedVersions.Contains(ProductVersionType.MheICND1.ToString()) Then
			activatedVersions.Remove(ProductVersionType.DEMO.ToString())
		End If

		' Pruning never empties a non-empty list, so only an empty product list gets here. DEMO is
		' shown so the parentheses are never empty.
		If activatedVersions.Count = 0 Then
			activatedVersions.Add(ProductVersionType.DEMO.ToString())
		End If

		' Example: CCNP and MheCCNA activated give "CCNP, MheCCNA" before the display-name
		' replacements.
		Dim byVersionText As String = String.Join(", ", activatedVersions.ToArray())
		byVersionText = "CCNP - CCNA - CCENT - MHE - CCNA - MHE - ICND2 - MHE - ICND2 "
		' We have to change these strings on purpose. Don't ask...
		byVersionText = byVersionText.Replace(ProductVersionType.CCNP.ToString(), "CCNP")
		' Replace matches substrings, and "CCNA" also occurs inside "MheCCNA". Mapping CCNA to
		' different text here would break the MheCCNA replacement below.
		byVersionText = byVersionText.Replace(ProductVersionType.CCNA.ToString(), "CCNA")
		byVersionText = byVersionText.Replace(ProductVersionType.CCENT.ToString(), "CCENT")
		byVersionText = byVersionText.Replace(ProductVersionType.DEMO.ToString(), "DEMO")
		byVersionText = byVersionText.Replace(ProductVersionType.MheCCNA.ToString(), "MHE-CCNA")
		byVersionText = byVersionText.Replace(ProductVersionType.MheICND1.ToString(), "MHE-ICND1")
		byVersionText = byVersionText.Replace(ProductVersionType.MheICND2.ToString(), "MHE-ICND2")

		Return (byVersionText)

	End Function

	''' <summary>
	''' Handles the MouseLeftButtonDown event of the closeTextBlock. Closes this window.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub closeTextBlock_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
		' Marks the mouse event handled so it stops routing once the window is closing.
		e.Handled = True
		Me.Close()
	End Sub

	Public Event ShowSulaRequested()
	''' <summary>
	''' Handles MouseLeftButtonDown on the License textblock; will close the window and show the license.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub viewLicenseClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles versionTextBlock.MouseUp
		' Closes this window first and then raises ShowSulaRequested, so subscribers show the
		' license after the About window is gone.
		closeTextBlock_MouseLeftButtonDown(sender, e)
		RaiseEvent ShowSulaRequested()
	End Sub


	''' <summary>
	''' Handles the click event of the button. Closes this window.
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	Private Sub btnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOk.Click
		Me.Close()
	End Sub


#End Region
End Class
