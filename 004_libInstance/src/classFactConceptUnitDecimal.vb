' Groups a fact's concept, unit and decimals into one value that can serve as a key. It is built
' either from given parts or by resolving an XBRL element through the instance's lookups, and
' Equals and GetHashCode both combine all three parts.
Imports clXBRL
Imports clXBRL.classXbrl.classXbrlElement

Public Class classFactConceptUnitDecimal

  Property concept As classConcepts.classConcept
  Property unit As classUnits.classUnit
  Property decimals As Double

  Public Sub New(concept As classConcepts.classConcept, unit As classUnits.classUnit, decimals As Double)
    Me.concept = concept
    Me.unit = unit
    Me.decimals = decimals
  End Sub

  Public Sub New(ByVal instance As classInstance, ByVal xbrl As classXbrl, ByVal element As classXbrl.classXbrlElement)

    Dim name As classXbrlName = Nothing

    instance.tryGetXbrlName(name, xbrl, element, False, False)
    ' When the concept lookup fails, the concept is set to Nothing so no partial result is kept;
    ' the unit lookup's result is not checked.
    If Not instance.tryGetConcept(concept, name, False) Then
      concept = Nothing
    End If
    instance.tryGetUnit(unit, element.unitRef, False)
    decimals = element.decimals

  End Sub

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    Dim compare As classFactConceptUnitDecimal = CType(obj, classFactConceptUnitDecimal)
    Return Object.Equals(concept, compare.concept) _
      AndAlso Object.Equals(unit, compare.unit) _
      AndAlso Object.Equals(decimals, compare.decimals)
  End Function

  ''' <summary>
  ''' Parts that are Nothing are left out of the XOR, so two keys with the same missing parts still
  ''' hash alike, matching Object.Equals, which treats two Nothings as equal.
  ''' </summary>
  Public Overrides Function GetHashCode() As Integer
    Dim hashCode As Integer = decimals.GetHashCode()
    If Not IsNothing(concept) Then hashCode = hashCode Xor concept.GetHashCode()
    If Not IsNothing(unit) Then hashCode = hashCode Xor unit.GetHashCode()
    Return hashCode
  End Function

  Public Overrides Function ToString() As String
    Return String.Format("concept:{0} unit:{1} decimals:{2}", concept, unit, decimals)
  End Function

End Class
