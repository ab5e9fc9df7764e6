' Die Tests rufen die Friend-Methoden von ProjectManagamentDataHandler und DRARODORGlobals direkt auf.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WelleRex.Tests")>
