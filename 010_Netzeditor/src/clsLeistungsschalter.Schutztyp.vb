' Holds the constant cAusschaltzeitLeistungsschalter, the enmSchutzTyp codes stored as integer
' text in the SchutzTyp parameter, and the flag behind VerschaltungPruefen.
Option Explicit On
Option Strict On

Imports SyviNor

Partial Public Class clsLeistungsschalter
    Inherits VerteilerObjekt

    Public Const cAusschaltzeitLeistungsschalter As Double = 0.04

    Public Enum enmSchutzTyp
        schutzUndefiniert = 0
        schutzUMZ = 1
        schutzAMZ = 2
        schutzUMZ_AMZ = 3
    End Enum


    ''' <summary>
    ''' Verschaltungsprüfungen durchführen?
    ''' </summary>
    Private _VerschaltungPrufen As Boolean


End Class
