using UnityEngine;
using Unity.Netcode;

/// <summary>
/// An abstract MonoBehavior used to allow unique input interpretations for individual client machines.
/// PlayerManager will disable or enable the behavior for processing user inputs. CPU Agents could also interperate these behaviors.
/// This is intended to be used on client machines to handle local inputs.
/// </summary>
public abstract class PlayerInputBinder : NetworkBehaviour
{
    /// <summary>
    /// Subclasses bind their local input here; this base class never calls it itself.
    /// </summary>
    public abstract void SetupInput();


}
