namespace teldarel.data
{
    /// <summary>Mix of an alternative: alternative n is bit n.</summary>
    public static class MMix
    {
        /// <summary>The plan alternative (the regular mix, without restructuring).</summary>
        public const Mix Plan = Mix.Regulaer;
        public static Mix FromIndex(int alternative) => alternative >= 0 && alternative < 31 ? (Mix)(1 << alternative) : Mix.None;
    }
}
