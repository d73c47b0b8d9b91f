' Stand-in for SellerStatement, the program that the updater starts: a plain window titled SellerStatement.
Imports System.Windows.Forms

Module SellerStatement
    Sub Main()
        Application.Run(New Form With {.Text = "SellerStatement"})
    End Sub
End Module
