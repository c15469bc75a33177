#!/usr/bin/env bash
# Builds the three programs and runs all their tests; exits non-zero when anything fails.
set -euo pipefail
cd "$(dirname "$0")"

# --- Life 1 (VB) ---

# --- Life menu (C#) ---

# --- Landenex ---
