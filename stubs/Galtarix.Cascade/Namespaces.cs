// Stand-in: namespaces of the host SDK and of the product's shared library that the BatchEditing
// files import without taking a type from them. A namespace exists only where it holds a type.
namespace Galtarix.Cascade.PDFDocument { public static class NamespaceMarker { } }
namespace Galtarix.Transformation.Shared.Exceptions { public static class NamespaceMarker { } }
namespace Galtarix.Transformation.Shared.Images { public static class NamespaceMarker { } }
namespace Galtarix.Transformation.Shared.PDF { public static class NamespaceMarker { } }
