/*
 * Declares an empty public class BaseAPI with no members.
 */
namespace Player
{
    
    public class BaseAPI
    {
        
    }

}
