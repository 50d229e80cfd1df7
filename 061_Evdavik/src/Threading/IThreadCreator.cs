/*
 * Factory contract that creates one ILoop for a given thread number.
 */
namespace Evdavik.Threading {
    public interface IThreadCreator {
        ILoop CreateLoop(int threadnr);
    }
}
