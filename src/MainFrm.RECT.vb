' Adds to the form a private structure that holds the four integer edges of a rectangle.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Management
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Interactions
Imports OpenQA.Selenium.Support.UI


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds edge positions rather than a size, so width would be Right minus Left; for example, 10
    ''' and 110 give 100.
    ''' </summary>
    Private Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

End Class
