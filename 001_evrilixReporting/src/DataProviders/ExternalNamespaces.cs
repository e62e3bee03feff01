// Namespaces that files of this part import (using) but whose types are not part of this code base.
// No type from them is used; the declarations only let the using directives resolve.
namespace evrilix.Reporting.Wrappers { }
namespace evrilix.Reporting.Tokenizer { }
namespace evrilix.Reporting.Diagnostics { }
namespace evrilix.Reporting.DataProviders.Properties { }
namespace LlParameterBinder { }
