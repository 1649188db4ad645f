Imports System.Resources

' The neutral resources (in this assembly) are the English texts.
<Assembly: NeutralResourcesLanguage("en")>
