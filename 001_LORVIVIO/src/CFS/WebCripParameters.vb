Namespace CFS
''' <summary>
''' Inputs of Section.WebCripCheck. Dir is a LoadDirections value (1 = dirY vertical, 2 = dirX);
''' P and M are the concentrated load and the moment at it, N the bearing length, Zend the
''' distance to the member end and Zload the clear distance to the next load.
''' </summary>
Friend Structure WebCripParameters
    Dim Dir As Short
    Dim P, M, N, Zend, Zload As Single
    Dim Fastened As Boolean 'flange fastened to the support
    Dim Spec As Short 'Specifications
End Structure
End Namespace
