Namespace Communs
    ''' <summary>
    ''' Codes of the rubriques of the reference model that the retirement helpers read by name:
    ''' the name holds the code (A_318727_... is rubrique 318727).
    ''' </summary>
    Public Enum CodeMaquette
        A_318727_Minimum_contributif = 318727
    End Enum

    ''' <summary>
    ''' Codes of the questions whose answers the retirement helpers read (key of
    ''' Calculateur.ReponsesAuxQuestions). 987 and 1243 come from the helpers' comments (A0987,
    ''' A1243); the codes of the other four are not in the code base: they stay negative, so that
    ''' no answer is found for them until the reference database gives their codes.
    ''' </summary>
    Public Enum QuestionEnum
        DepartAgeAnticipeRegPrinc = 987
        DateDepartFp = 1243
        SuiteMafOrganic = -1
        RetraiteAnticipeOrganic = -2
        CarriereDansRegimeGeneral = -3
        MdaDepartCarriereContinueRG = -4
    End Enum
End Namespace
