// Stand-in for the maker's SellaVia.Kernel library (not available): the contract of a program that
// the kernel starts.
namespace SellaVia.Kernel
{
    /// <summary>A program the kernel runs; Main is called on the thread that shows its windows.</summary>
    public interface IMain
    {
        void Main(string[] args);
    }
}
