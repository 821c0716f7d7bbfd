namespace ecrmini
{
    /// <summary>
    /// The interface of the T400 register's driver (COM ecrmini.t400): t400me takes a text command
    /// and overwrites it with the register's reply.
    /// </summary>
    public interface t400
    {
        void t400me(ref string command);
    }
}
