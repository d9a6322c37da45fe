namespace Telbebex.Hardware.USB.Classes.Messaging
{
    /// <summary>
    /// The dongle's functions. Each value is the command code that a query sends in its first byte.
    /// </summary>
    internal enum DongleValues : byte
    {
        /// <summary>Seeds the dongle's generator with the parameter. PrepareQueue leaves one slot at
        /// this default value, so every round sends it once.</summary>
        Seed = 0,
        /// <summary>Answers 8 random bytes.</summary>
        Random,
        /// <summary>Answers the parameter's bytes moved one place to the left, the first going last.</summary>
        RotateLeft,
        /// <summary>Answers the parameter's bytes moved one place to the right, the last going first.</summary>
        RotateRight,
        /// <summary>Answers the parameter, read as one number, plus one.</summary>
        IncreaseWithParameter,
        /// <summary>Answers the parameter, read as one number, minus one.</summary>
        DecreaseWithParameter,
        /// <summary>Answers the parameter, read as one number, negated (two's complement).</summary>
        Negative,
        /// <summary>Answers each byte of the parameter doubled, keeping its low eight bits.</summary>
        DigitDouble,
        /// <summary>Answers the dongle's 8 flag bytes.</summary>
        Flags,
        /// <summary>Answers the dongle's serial number (8 characters) and its version (2 characters).</summary>
        Did
    }
}
