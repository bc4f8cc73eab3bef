/*
 * A unit of work run by Execute, with a settable completion flag.
 */
namespace BM3Infrastructure.Transactions;

public interface ITransaction
{
    bool IsCompleted { get; set; }
    void Execute();
}
