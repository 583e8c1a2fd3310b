Namespace Global.new_article_model

    ''' <summary>
    ''' The kind of source object an XmlForm describes; the values are those of Access's
    ''' AcObjectType.
    ''' </summary>
    Public Enum enuAccessObjectType
        acTable = 0
        acQuery = 1
        acForm = 2
        acReport = 3
        acMacro = 4
    End Enum

    ''' <summary>
    ''' Levels of the XML tree: the controls directly on a form or report are level 1.
    ''' </summary>
    Public Enum enuXRTConstant
        cllFormControls = 1
    End Enum

End Namespace
