/*
 * Implemented by data holders that fill themselves from service arguments.
 */
namespace Utils.Communication

{
    public interface IDataBlock
    {
        void FromContract(IServiceArguments contract);
    }
}
