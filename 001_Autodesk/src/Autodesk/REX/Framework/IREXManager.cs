namespace Autodesk.REX.Framework
{
    /// <summary>
    /// Base of the manager interfaces; the manager's calls are declared on IREXManager2.
    /// </summary>
    public interface IREXManager
    {
    }
}
