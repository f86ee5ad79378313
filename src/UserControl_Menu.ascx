<%@ Control Language="vb" AutoEventWireup="false" Inherits="UserControl_Menu" %>
<div style="background-color:#336699; color:#ffffff; padding:6px; font-weight:bold;">Inventory</div>
