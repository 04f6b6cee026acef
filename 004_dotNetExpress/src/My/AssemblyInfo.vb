Imports System.Runtime.CompilerServices

' The modules are Friend; the test project calls them directly.
<Assembly: InternalsVisibleTo("dotNetExpress.Tests")>
