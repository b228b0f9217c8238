using System.Reflection;

[assembly: AssemblyVersion("3.1.0.0")]

namespace REX.Sample
{
    /// <summary>The module's extension, loaded by its name.</summary>
    public class Application
    {
    }

    /// <summary>The product object that product.xml names.</summary>
    public class Product
    {
    }
}
