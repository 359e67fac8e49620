using UnityEngine;
using Unity.Netcode;

/// <summary>
/// A general Player object to control a unit. Must be managed by a PlayerController.
/// </summary>
public abstract class Player : NetworkBehaviour
{

    public delegate void CustomEventHandler(Player value);
    public bool enableUpdate = true;



    /// <summary>
    /// Only stores the flag; it does not change the component's enabled state.
    /// </summary>
    public void SetEnabled(bool state)
    {
        enableUpdate = state;
    }

    /// <summary>
    /// Will be called when unit has died
    /// </summary>
    public virtual event CustomEventHandler OnDeathEvent;

    /// <summary>
    /// Will be called when unit has won the round.
    /// </summary>
    public virtual event CustomEventHandler OnVictoryEvent;

    public override void OnNetworkSpawn()
    {
        base.OnNetworkSpawn();
    }

    /// <summary>
    /// Overrides should call the base method so subscribers still get the event. With no
    /// subscribers nothing is raised.
    /// </summary>
    protected virtual void OnDeath()
    {
        OnDeathEvent?.Invoke(this);
    }

    protected virtual void OnVictory()
    {
        OnVictoryEvent?.Invoke(this);
    }
}
