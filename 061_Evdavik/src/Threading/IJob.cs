/*
 * Two job contracts: a plain Run, and a Run taking typed data.
 */
namespace Evdavik.Threading {
    public interface IJob{
        void Run();
    }

    public interface IJobWithThreadedData<T> {
        void Run(T param);
    }
}
