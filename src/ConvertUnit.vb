''' <summary>
''' Multiplies by exLimit, or divides by it to undo that.
''' </summary>
Public Class ConvertUnit
    Function VOL2LEL(ByVal vol As Single, ByVal exLimit As Single) As Single
        VOL2LEL = vol * exLimit
    End Function

    Function LEL2VOL(ByVal lel As Single, ByVal exLimit As Single) As Single
        ' Zero exLimit gives Infinity or NaN, not an exception.
        LEL2VOL = lel / exLimit
    End Function
End Class
