''' <summary>
''' The COM interface of the pivot window: charge opens it on the caller's data, lecture on a saved
''' cube, ferme closes it.
''' </summary>
Public Interface i_sg_cube
    Sub charge()
    Sub ferme()
    Sub lecture()
End Interface
