namespace Evdavik.Destiny
{
    public sealed partial class Dispenser
    {
        /// <summary>
        /// Adds a generation at the end (Append) or in front (Prepend); the first allocator that
        /// can buffer samples becomes the buffer provider, as in the constructor.
        /// </summary>
        private void InsertGeneration(GenerationOrder order, SampleGeneration generation)
        {
            if (order == GenerationOrder.Prepend) generations.Insert(0, generation);
            else generations.Add(generation);
            if (Buffer == null) Buffer = generation.provider as ISampleBufferProvider;
        }
    }
}
