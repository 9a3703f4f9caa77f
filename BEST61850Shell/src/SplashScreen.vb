Imports System.Windows.Forms

Imports Basler.Utilities

Public Class SplashScreen

#Region " Types "
  ''' <summary>
  ''' Defines the product information to display on the splash screen.
  ''' </summary>
  Public Structure SplashScreenInfo
    ''' <summary>
    ''' The name of the company.
    ''' </summary>
    Public CompanyName As String

    ''' <summary>
    ''' The name of the product.
    ''' </summary>
    Public ProductName As String

    ''' <summary>
    ''' The version of the application.
    ''' </summary>
    Public Version As String

    ''' <summary>
    ''' The span of years each of which this app was in development;  e.g. 2009-2012.
    ''' </summary>
    Public CopyrightYears As String
  End Structure
#End Region

  ''' <summary>
  ''' Initializes the control with information about the product.
  ''' </summary>
  ''' <param name="info">Information about the product to be shown.</param>
  Public Sub Initialize(info As SplashScreenInfo)
    Me.uiCompanyImage.Image = ResourceUtilities.GetEmbeddedImage("BElogoVERTICAL_white.gif")
    Me.uiCompany.Text = info.CompanyName
    Me.uiProduct.Text = info.ProductName
    ' ProductName must contain this marker. Find returns -1 otherwise, and a negative
    ' SelectionStart is rejected. Only the paragraph holding the marker is centred.
    Me.uiProduct.SelectionStart = Me.uiProduct.Find("BEST61850™")
    Me.uiProduct.SelectionAlignment = System.Windows.Forms.HorizontalAlignment.Center
    Me.uiVersion.Text = String.Format("Version {0}", info.Version)
    Me.uiCopyright.Text = String.Format("Copyright © {0}, {1}", info.CopyrightYears, info.CompanyName)
  End Sub
End Class
